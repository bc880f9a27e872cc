/*
 * Carries the session side of the XCP box: CONNECT, DISCONNECT, user commands, seed and key,
 * memory reads and writes, the fault log, parameter download and commit, and version read-out.
 * Every request ends in XCPCommand, which builds the packet and passes it to the bus class's
 * TransferData. Connect stores the box's limits in SConnectInfo, and Read and Write size their
 * UPLOAD and DOWNLOAD chunks from them, so Connect should come first. Several methods raise
 * ReadTimeout for one command and restore it in a finally block. DeviceUnlocked is set by the seed
 * and key exchange and cleared by a factory commit.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.Base.CB
{
    /// <summary>
    /// Session part of ControlBoxXCP: connect, memory access through SET_MTA/UPLOAD/DOWNLOAD, user
    /// commands, seed and key, parameter download and commit, version read-out.
    /// </summary>
    public partial class ControlBoxXCP
    {
        #region "Types"

        /// <summary>Key algorithm of GET_SEED/UNLOCK.</summary>
        public enum ESeedType
        {
            /// <summary>
            /// The member's value is XORed into every key byte in XCPUnlockProtectedRessource, so
            /// STANDARDXCP (0) leaves seed XOR pattern unchanged; reordering the members changes
            /// the keys.
            /// </summary>
            STANDARDXCP,
            DYNAMIC_MOTION_SYSTEM,
            LOGICDRIVE,
        }

        /// <summary>COMM_MODE_OPTIONAL bits of GET_COMM_MODE_INFO.</summary>
        [Flags]
        public enum ECOMM_MODE_OPTIONALS : byte
        {
            NONE = 0x00,
            MASTER_BLOCK_MODE = 0x01,
            INTERLEAVED_MODE = 0x02,
            IDENTIFICATION = 0x80,
        }

        #endregion

        #region "User commands (USER_CMD 0xF1 + sub command)"

        /// <summary>
        /// Unlike the sub command arrays below, this holds a whole packet including the command
        /// code; the user command arrays hold only the sub command byte that XCPUserCommand sends
        /// after CC_USER_CMD.
        /// </summary>
        protected internal static readonly byte[] CMD_CONNECT = new byte[] { CC_CONNECT, 0x00 };
        /// <summary>
        /// Each sub command is a one byte array; callers that need parameters build a new array
        /// from element [0] and append them, as BeginParameterDownloadInternal does.
        /// </summary>
        protected internal static readonly byte[] CMD_USER_COMMAND_BEGIN_FACTORY_PARAMETER_DOWNLOAD = new byte[] { 0x01 };
        protected internal static readonly byte[] CMD_USER_COMMAND_COMMIT_FACTORY_PARAMETERS = new byte[] { 0x02 };
        protected internal static readonly byte[] CMD_USER_COMMAND_BEGIN_ADAPTIVE_PARAMETER_DOWNLOAD = new byte[] { 0x03 };
        protected internal static readonly byte[] CMD_USER_COMMAND_COMMIT_ADAPTIVE_PARAMETERS = new byte[] { 0x04 };
        protected internal static readonly byte[] CMD_USER_COMMAND_RELOAD_DEFAULT_ADAPTIVE_PARAMETERS = new byte[] { 0x05 };
        protected internal static readonly byte[] CMD_USER_COMMAND_DO_S0 = new byte[] { 0x06 };
        protected internal static readonly byte[] CMD_USER_COMMAND_RESET = new byte[] { 0x07 };
        protected internal static readonly byte[] CMD_USER_COMMAND_READ_SINGLE_PARAMETER = new byte[] { 0x08 };
        protected internal static readonly byte[] CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER = new byte[] { 0x09 };
        protected internal static readonly byte[] CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER = new byte[] { 0x0A };
        protected internal static readonly byte[] CMD_USER_COMMAND_PARAMETER_COMMIT = new byte[] { 0x0B };
        protected internal static readonly byte[] CMD_USER_COMMAND_BEGIN_PARAMETER_DOWNLOAD = new byte[] { 0x0C };

        #endregion

        #region "Settings"

        /// <summary>
        /// Milliseconds; TransferRawPacket and WaitForBytesReceived use this as their read
        /// deadline, so a temporary change through ReadTimeout applies to every transfer until it
        /// is restored.
        /// </summary>
        protected internal int iTimeoutRead = 1000;
        /// <summary>
        /// Besides the property, TransferDataTransferDataTimeoutWait uses it as the lowest read
        /// timeout for its answer.
        /// </summary>
        protected internal int iTimeoutWrite = 1000;
        protected internal int iTransferRetriesData = 3;
        protected internal int iTransferRetriesRawPacket = 3;
        /// <summary>
        /// The mode byte that Connect and IsAlive send with CONNECT.
        /// </summary>
        protected internal EConnectMode oConnectMode = EConnectMode.Normal;

        public int ReadTimeout
        {
            get { return this.iTimeoutRead; }
            set { this.iTimeoutRead = value; }
        }

        public int WriteTimeout
        {
            get { return this.iTimeoutWrite; }
            set { this.iTimeoutWrite = value; }
        }

        public int TransferRetriesData
        {
            get { return this.iTransferRetriesData; }
            set { this.iTransferRetriesData = value; }
        }

        public int TransferRetriesRawPacket
        {
            get { return this.iTransferRetriesRawPacket; }
            set { this.iTransferRetriesRawPacket = value; }
        }

        /// <summary>A data transfer that got an error packet is tried again too.</summary>
        public bool TransferRetriesDataOnErrorReturn { get; set; }

        public int ConnectionCheckTimeout { get; set; } = 100;

        /// <summary>
        /// Used as the read timeout while PROGRAM_START waits for its answer in EnterBootloader.
        /// </summary>
        public int EnterBootloaderTimeout { get; set; } = 1000;

        /// <summary>The receive buffer is kept before a transfer (DAQ packets may be waiting in it).</summary>
        public bool DontClearBuffer { get; set; }

        public EConnectMode ConnectMode
        {
            get { return this.oConnectMode; }
            set { this.oConnectMode = value; }
        }

        /// <summary>Set once a seed and key exchange succeeded; a commit clears it.</summary>
        public bool DeviceUnlocked { get; set; }

        /// <summary>
        /// A public field rather than a property, so Connect and IsAlive can pass it directly as
        /// the out argument of XCPConnect. Read and Write take their chunk size from
        /// MaxCommandTransferObjectSize and fall back to 8 when it is too small.
        /// </summary>
        public StructConnectInfo SConnectInfo;

        public StructGetCommModeInfo SGetCommModeInfo;

        #endregion

        #region "Connect"

        /// <summary>CONNECT; fills SConnectInfo from the response.</summary>
        internal SCommunicationError XCPConnect(EConnectMode eMode, out StructConnectInfo oConnectInfo)
        {
            // Sends a single CONNECT with no wake-up burst.
            return XCPConnect(eMode, out oConnectInfo, 1);
        }

        /// <summary>CONNECT; on a serial port the command goes out iCommandCounter times in a row (wake-up burst).</summary>
        internal SCommunicationError XCPConnect(EConnectMode eMode, out StructConnectInfo oConnectInfo, int iCommandCounter)
        {
            // Preloaded with the stored info, so a failed or short response leaves the caller with
            // the previous values instead of a blank struct.
            oConnectInfo = this.SConnectInfo;
            // The bus class can prepare the port here; when the hook fails, nothing is sent.
            SCommunicationError oError = PreXCPConnectHook();
            if (oError.IsError) return oError;
            // The expected 8 bytes are PID, resource, comm mode basic, max CTO, max DTO (two
            // bytes), protocol layer and transport layer version.
            oError = XCPCommand(CC_CONNECT, new byte[] { (byte)eMode }, out byte[] r, 8, iCommandCounter);
            if (!oError.IsError && r.Length >= 8)
            {
                // MaxDataTransferObjectSize is read low byte first: r[4]=0x08, r[5]=0x01 gives
                // 0x0108 = 264.
                oConnectInfo = new StructConnectInfo
                {
                    Resource = (ERESOURCE)r[1],
                    CommModeBasic = r[2],
                    MaxCommandTransferObjectSize = r[3],
                    MaxDataTransferObjectSize = r[4] | (r[5] << 8),
                    ProtocolLayerVersion = r[6],
                    TransportLayerVersion = r[7],
                };
            }
            // A response shorter than 8 bytes still returns the command's OK, with oConnectInfo
            // unchanged.
            return oError;
        }

        public override SCommunicationError Connect()
        {
            return XCPConnect(this.oConnectMode, out this.SConnectInfo);
        }

        public override SCommunicationError Disconnect()
        {
            return XCPDisconnect();
        }

        /// <summary>
        /// The liveness check is a full CONNECT, so it also overwrites SConnectInfo; any error
        /// means not alive.
        /// </summary>
        public override bool IsAlive()
        {
            return !XCPConnect(this.oConnectMode, out this.SConnectInfo).IsError;
        }

        internal SCommunicationError XCPDisconnect()
        {
            // Only the one byte PID of the answer is read.
            SCommunicationError oError = XCPCommand(CC_DISCONNECT, null, out _, 1);
            // The hook runs even when DISCONNECT failed; the command's error takes priority over
            // the hook's.
            SCommunicationError oHook = PostXCPDisconnectHook();
            return oError.IsError ? oError : oHook;
        }

        #endregion

        #region "User command"

        /// <summary>USER_CMD with aCommand (sub command and data); iBytesToRead bytes of the answer after the PID.</summary>
        internal SCommunicationError XCPUserCommand(byte[] aCommand, out byte[] aReadData, int iBytesToRead)
        {
            // Lets the bus class adjust its timing before every user command.
            UserCmdCommunicationTiming();
            // One byte more than asked, for the PID at the front of the answer.
            SCommunicationError oError = XCPCommand(CC_USER_CMD, aCommand, out byte[] r, iBytesToRead + 1);
            // Empty on error or when the answer holds only the PID. With iBytesToRead 1, 2 bytes
            // are requested, and an answer [0xFF, x] gives aReadData [x]. On LIN, XCPCommand asks
            // for 8 bytes, so more data can come back.
            aReadData = new byte[0];
            if (!oError.IsError && r.Length > 1)
            {
                aReadData = new byte[r.Length - 1];
                Array.Copy(r, 1, aReadData, 0, aReadData.Length);
            }
            return oError;
        }

        internal SCommunicationError XCPUserCommand(byte[] aCommand)
        {
            // Asks for no data; only the PID byte is read.
            return XCPUserCommand(aCommand, out _, 0);
        }

        public override SCommunicationError UserCommand(byte[] aUserCommand, out byte[] aReceivedData, int iDataBytesToReceive)
        {
            return XCPUserCommand(aUserCommand, out aReceivedData, iDataBytesToReceive);
        }

        public override SCommunicationError UserCommand(byte[] aCommand)
        {
            return XCPUserCommand(aCommand);
        }

        /// <summary>Adapter boxes: switches the tunnel to a device behind the adapter (bridge on/off) or sets its operation mode.</summary>
        public SCommunicationError ManageAdapterInterface(ECMD_USER_SUB_COMMAND_MANAGE_ADAPTER_INTERFACE_OPERATION_MODE eOperation, ECMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS eSetting)
        {
            // The operation byte takes the place of the sub command and the setting follows it.
            // For example, MANAGE_ADAPTER_INTERFACE_BRIDGE with BRIDGE_ENABLE sends USER_CMD 0x02
            // 0x01.
            return XCPUserCommand(new byte[] { (byte)eOperation, (byte)eSetting });
        }

        /// <summary>
        /// Data transfer of a whole command (handset protocols tunnelled over XCP); the answer is read as
        /// far as the box sends it.
        /// </summary>
        internal SCommunicationError TransferData(byte[] aDataToSend, out byte[] aDataToReceive, int intBurstCount)
        {
            // Asks for 0 bytes and leaves the answer length to the bus class's TransferData
            // override.
            return TransferData(aDataToSend, aDataToSend.Length, out aDataToReceive, 0, intBurstCount);
        }

        /// <summary>As TransferData, with the read timeout held for the answer while DAQ data may arrive in between.</summary>
        internal SCommunicationError TransferDataTransferDataTimeoutWait(byte[] aDataToSend, out byte[] aDataToReceive, int intBurstCount)
        {
            int iOldTimeout = this.ReadTimeout;
            try
            {
                // For example, read 1000 and write 3000 gives 3000 for this transfer; a read
                // timeout already above the write timeout is kept.
                this.ReadTimeout = Math.Max(this.ReadTimeout, this.iTimeoutWrite);
                return TransferData(aDataToSend, aDataToSend.Length, out aDataToReceive, 0, intBurstCount);
            }
            finally
            {
                // Restored in finally, so an exception in the transfer cannot leave the raised
                // timeout in place for later commands.
                this.ReadTimeout = iOldTimeout;
            }
        }

        #endregion

        #region "Seed and key"

        /// <summary>
        /// GET_SEED for the resource, key = seed XOR the seed pattern (repeated), UNLOCK. Nothing is sent
        /// when the box reports the resource unprotected (seed length 0).
        /// </summary>
        internal SCommunicationError XCPUnlockProtectedRessource(ERESOURCE eResource, byte[] aSeedPattern, ESeedType eSeedType)
        {
            // The answer holds the seed length and a four byte seed.
            SCommunicationError oError = XCPCommand(CC_GET_SEED, new byte[] { 0x00, (byte)eResource }, out byte[] r, 6);
            // On error, r is not looked at and DeviceUnlocked keeps its value.
            if (oError.IsError) return oError;
            // The seed length is byte 1; an answer with only the PID counts as length 0, that is,
            // unprotected.
            int iSeedLength = (r.Length > 1) ? r[1] : 0;
            if (iSeedLength == 0)
            {
                // An unprotected resource counts as unlocked without sending UNLOCK.
                this.DeviceUnlocked = true;
                return oError;
            }
            // Clamps to the seed bytes actually received: a reported length of 6 in a 6 byte
            // answer leaves 4 usable bytes.
            iSeedLength = Math.Min(iSeedLength, r.Length - 2);
            byte[] aKey = new byte[iSeedLength];
            for (int i = 0; i < iSeedLength; i++)
            {
                // The pattern repeats cyclically over the seed; a null or empty pattern
                // contributes 0.
                byte bPattern = (aSeedPattern != null && aSeedPattern.Length > 0) ? aSeedPattern[i % aSeedPattern.Length] : (byte)0;
                // Example: seed byte 0x5A, pattern byte 0x0F, DYNAMIC_MOTION_SYSTEM (1): 0x5A^0x0F
                // = 0x55, then ^0x01 = 0x54.
                aKey[i] = (byte)(r[2 + i] ^ bPattern ^ (byte)eSeedType);
            }
            oError = XCPUnlock(aKey, out ERESOURCE eStatus);
            // Unlocked only when the returned protection status no longer has the requested
            // resource's bits. For example, asking for CalibrationAndPaging (0x01) with status
            // 0x10 gives 0x10 & 0x01 = 0, so the device counts as unlocked.
            this.DeviceUnlocked = !oError.IsError && (eStatus & eResource) == 0;
            return oError;
        }

        #endregion

        #region "Memory access"

        /// <summary>Address extension that stands for a data location.</summary>
        protected virtual EAddressExtension GetAddressExtension(EDataLocation eDataLocation)
        {
            // All parameter-like locations share the EEPROM extension and are told apart only by
            // address; any location not listed goes to RAM. The method is virtual, so bus classes
            // can remap locations.
            switch (eDataLocation)
            {
                case EDataLocation.ID: return EAddressExtension.ID;
                case EDataLocation.FAULT_MEMORY: return EAddressExtension.FAULT_MEMORY;
                case EDataLocation.FLASH: return EAddressExtension.FLASH;
                case EDataLocation.PARAMETER_GLOBAL:
                case EDataLocation.PARAMETER_LOCAL:
                case EDataLocation.EEPROM:
                case EDataLocation.FACTORY_PARAMETER:
                case EDataLocation.FACTORY:
                case EDataLocation.FactoryImage:
                case EDataLocation.LOGICDRIVE_ADAPTIVE:
                case EDataLocation.NVDATA:
                    return EAddressExtension.EEPROM;
                default: return EAddressExtension.RAM;
            }
        }

        /// <summary>SET_MTA and UPLOAD in pieces the transfer object allows.</summary>
        public override SCommunicationError Read(EDataLocation EDataLocation, out byte[] aReadData, long lAddress, int iBytesToRead)
        {
            // Allocated at full length up front, so bytes not delivered by short answers stay 0.
            // On an error return, the array holds what was read so far.
            aReadData = new byte[iBytesToRead];
            // Set once: UPLOAD advances the box's MTA, so consecutive chunks continue without
            // another SET_MTA.
            SCommunicationError oError = XCPSetMTA(GetAddressExtension(EDataLocation), lAddress);
            if (oError.IsError) return oError;
            // The chunk is the CTO size minus the PID byte. For CTO 8, 20 bytes are read as 7, 7
            // and 6. Math.Max keeps the chunk at 1 or more, so the loop always progresses.
            int iChunk = Math.Max(1, ((this.SConnectInfo.MaxCommandTransferObjectSize > 1) ? this.SConnectInfo.MaxCommandTransferObjectSize : 8) - 1);
            int iDone = 0;
            while (iDone < iBytesToRead)
            {
                int iNow = Math.Min(iChunk, iBytesToRead - iDone);
                // The parameter is the byte count; the answer is PID plus data.
                oError = XCPCommand(CC_UPLOAD, new byte[] { (byte)iNow }, out byte[] r, iNow + 1);
                if (oError.IsError) return oError;
                // Copies no more than was received; extra bytes, such as the rest of an 8 byte LIN
                // frame, are ignored.
                Array.Copy(r, 1, aReadData, iDone, Math.Min(iNow, r.Length - 1));
                iDone += iNow;
            }
            // Reports the count requested, not the bytes actually received. A request of 0 bytes
            // sends only SET_MTA and returns OK with 0.
            return new SCommunicationError(ECommunicationError.OK, iDone);
        }

        /// <summary>The parameter image (address only): the global parameters.</summary>
        public override SCommunicationError Read(out byte[] aReadData, long lAddress, int iBytesToRead)
        {
            return Read(EDataLocation.PARAMETER_GLOBAL, out aReadData, lAddress, iBytesToRead);
        }

        public override SCommunicationError ReadID(out byte[] aReadData, Enum lAddress, int iBytesToRead)
        {
            // The enum's numeric value is used as the address within the ID area.
            return Read(EDataLocation.ID, out aReadData, Convert.ToInt64(lAddress), iBytesToRead);
        }

        /// <summary>SET_MTA and DOWNLOAD in pieces the transfer object allows.</summary>
        public override SCommunicationError Write(EDataLocation EDataLocation, byte[] aWriteData, long lAddress, int iBytesToWrite)
        {
            // The unlock depends on the location and is virtual; the base unlocks calibration for
            // every location.
            SCommunicationError oError = UnlockProtectedRessourceDataLocation(EDataLocation);
            if (oError.IsError) return oError;
            oError = XCPSetMTA(GetAddressExtension(EDataLocation), lAddress);
            if (oError.IsError) return oError;
            // Minus the PID and the count byte: CTO 8 gives 6 data bytes per DOWNLOAD, so 14 bytes
            // go out as 6, 6 and 2.
            int iChunk = Math.Max(1, ((this.SConnectInfo.MaxCommandTransferObjectSize > 2) ? this.SConnectInfo.MaxCommandTransferObjectSize : 8) - 2);
            int iDone = 0;
            while (iDone < iBytesToWrite)
            {
                int iNow = Math.Min(iChunk, iBytesToWrite - iDone);
                // Count byte plus data; with the command code, the packet is iNow + 2 bytes, which
                // fits the CTO.
                byte[] aParam = new byte[iNow + 1];
                aParam[0] = (byte)iNow;
                // aWriteData must hold at least iBytesToWrite bytes, or Array.Copy throws.
                Array.Copy(aWriteData, iDone, aParam, 1, iNow);
                oError = XCPCommand(CC_DOWNLOAD, aParam, out _, 1);
                if (oError.IsError) return oError;
                iDone += iNow;
                // After each chunk the bus class can ask for a pause; the base never asks.
                if (XCPCheckDownloadTiming(iDone, iChunk))
                {
                    XCPSetDownloadTiming(true);
                }
            }
            return new SCommunicationError(ECommunicationError.OK, iDone);
        }

        /// <summary>The parameter image (address only): the global parameters.</summary>
        public override SCommunicationError Write(byte[] aWriteData, long lAddress, int iBytesToWrite)
        {
            return Write(EDataLocation.PARAMETER_GLOBAL, aWriteData, lAddress, iBytesToWrite);
        }

        #endregion

        #region "Fault log"

        protected internal static readonly byte[] CMD_USER_COMMAND_CLEAR_FAULTS = new byte[] { 0x0D };

        /// <summary>
        /// Assembles the ID bytes low byte first into an int; a failed read leaves iValue at 0.
        /// </summary>
        private SCommunicationError ReadIDNumber(ECBIDData eID, int iBytes, out int iValue)
        {
            iValue = 0;
            SCommunicationError oError = ReadID(out byte[] a, eID, iBytes);
            if (!oError.IsError)
            {
                // Walks from the highest index down: a = [0x34, 0x12] gives 0x1234 = 4660.
                // Math.Min guards against a short answer.
                for (int i = Math.Min(iBytes, a.Length) - 1; i >= 0; i--)
                {
                    iValue = (iValue << 8) | a[i];
                }
            }
            return oError;
        }

        /// <summary>Number of entries in the fault log (ID CURRENT_NUMBER_OF_FAULTS, 16 bit).</summary>
        public override SCommunicationError ReadNumberOfLoggedFaults(out int iLoggedFaults)
        {
            return ReadIDNumber(ECBIDData.CURRENT_NUMBER_OF_FAULTS, 2, out iLoggedFaults);
        }

        /// <summary>Length of one fault entry (ID FAULT_ENTRY_LENGTH, 16 bit).</summary>
        public override SCommunicationError ReadFaultEntryLength(out int iFaultEntryLength)
        {
            return ReadIDNumber(ECBIDData.FAULT_ENTRY_LENGTH, 2, out iFaultEntryLength);
        }

        /// <summary>Version of the diagnosis the entries are coded in (ID DIAG_VERSION).</summary>
        public override SCommunicationError ReadFaultEntryDiagVersion(out Version DiagVersion)
        {
            // ReadVersion turns a failed read into 0.0, so this always reports OK.
            DiagVersion = ReadVersion(ECBIDData.DIAG_VERSION);
            return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>Entry iFaultEntryNumber of the fault memory; a length below 1 is read from the box first.</summary>
        public override SCommunicationError ReadFaultEntry(out byte[] aDataRead, int iFaultEntryNumber, ref int iFaultEntryLength)
        {
            aDataRead = new byte[0];
            // The ref length lets the caller reuse it: a 0 is replaced by the box's length and
            // handed back, so a series reads the length only once.
            if (iFaultEntryLength < 1)
            {
                SCommunicationError oLengthError = ReadFaultEntryLength(out iFaultEntryLength);
                if (oLengthError.IsError) return oLengthError;
            }
            // The entry number is passed as the address in FAULT_MEMORY, not multiplied by the
            // entry length.
            return Read(EDataLocation.FAULT_MEMORY, out aDataRead, iFaultEntryNumber, iFaultEntryLength);
        }

        /// <summary>All entries of the fault log with the diagnosis version they are coded in.</summary>
        public override SCommunicationError ReadFaultEntries(out List<Base.DataTypes.Fault.StructFaultEntry> SFaultEntries)
        {
            // Assigned first, so on a failure part way through the caller keeps the entries read
            // up to that point.
            SFaultEntries = new List<Base.DataTypes.Fault.StructFaultEntry>();
            SCommunicationError oError = ReadNumberOfLoggedFaults(out int iNumberOfFaults);
            if (oError.IsError) return oError;
            // The result is ignored; a failed read gives version 0.0.
            ReadFaultEntryDiagVersion(out Version oDiagVersion);
            // Starting at 0 makes the first ReadFaultEntry fetch the length; later entries reuse
            // it.
            int iLength = 0;
            for (int i = 0; i < iNumberOfFaults; i++)
            {
                oError = ReadFaultEntry(out byte[] aEntry, i, ref iLength);
                if (oError.IsError) return oError;
                SFaultEntries.Add(new Base.DataTypes.Fault.StructFaultEntry
                {
                    DiagVersion = oDiagVersion,
                    DeviceClass = this.DeviceClassType,
                    CurrentFaultEntryNumber = i,
                    Data = aEntry,
                });
            }
            // AffectedDataBytesOrElements carries the number of entries.
            return new SCommunicationError(ECommunicationError.OK, iNumberOfFaults);
        }

        public override SCommunicationError ClearFaultMemory()
        {
            return XCPUserCommand(CMD_USER_COMMAND_CLEAR_FAULTS);
        }

        #endregion

        #region "Parameter download and commit"

        /// <summary>Typed begin of a parameter download (user command with the parameter type).</summary>
        protected SCommunicationError BeginParameterDownloadInternal(EParameterTypes eParameterType)
        {
            // Two bytes: the BEGIN_PARAMETER_DOWNLOAD sub command, then the parameter type.
            byte[] aCmd = new byte[] { CMD_USER_COMMAND_BEGIN_PARAMETER_DOWNLOAD[0], (byte)eParameterType };
            return BeginParameterDownloadBase(aCmd);
        }

        /// <summary>Sends a begin-download user command and waits for the answer.</summary>
        protected SCommunicationError BeginParameterDownloadBase(byte[] aCommand)
        {
            int iOldTimeout = this.ReadTimeout;
            try
            {
                // The raised timeout covers only the user command; it is restored before the post
                // hook runs.
                this.ReadTimeout = this.BeginParameterDownloadTimeout;
                SCommunicationError oError = XCPUserCommand(aCommand);
                if (oError.IsError) return oError;
            }
            finally
            {
                this.ReadTimeout = iOldTimeout;
            }
            // Reached only when the command succeeded.
            return ParameterBeginPostHook();
        }

        /// <summary>Typed commit; on success the bus class' post hook runs (S0 reset, finalisation).</summary>
        protected SCommunicationError ParameterCommitInternal(EParameterTypes eParameterType, bool bAvoidS0, out EXCPCommitErrors oCommitError)
        {
            byte[] aCmd = new byte[] { CMD_USER_COMMAND_PARAMETER_COMMIT[0], (byte)eParameterType };
            // Only the factory type clears DeviceUnlocked in ParameterCommitBase.
            SCommunicationError oError = ParameterCommitBase(aCmd, eParameterType == EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, out oCommitError);
            if (oError.IsError) return oError;
            // On success, the hook sets oCommitError again; the base hook reports XCP_COMMIT_OK.
            return ParameterCommitSuccessPostHook(eParameterType, bAvoidS0, out oCommitError);
        }

        /// <summary>
        /// Sends a commit user command; the box answers with the commit result byte
        /// (EXCPCommitErrors), anything but XCP_COMMIT_OK fails as COMLIB_CB_ERROR.
        /// </summary>
        protected SCommunicationError ParameterCommitBase(byte[] aCommand, bool bFactory, out EXCPCommitErrors oCommitError)
        {
            // Stays NONE when the box returns no result byte, and that case counts as success.
            oCommitError = EXCPCommitErrors.NONE;
            int iOldTimeout = this.ReadTimeout;
            SCommunicationError oError;
            try
            {
                this.ReadTimeout = this.ParameterCommitTimeout;
                // One result byte after the PID.
                oError = XCPUserCommand(aCommand, out byte[] aAnswer, 1);
                if (!oError.IsError && aAnswer.Length > 0)
                {
                    oCommitError = (EXCPCommitErrors)aAnswer[0];
                    if (oCommitError != EXCPCommitErrors.XCP_COMMIT_OK)
                    {
                        // The box's code stays in oCommitError: an answer of 0x04 gives NoConfig
                        // and COMLIB_CB_ERROR.
                        oError = new SCommunicationError(ECommunicationError.COMLIB_CB_ERROR);
                    }
                }
            }
            finally
            {
                this.ReadTimeout = iOldTimeout;
            }
            // Runs after the finally block and whether or not the commit succeeded.
            if (bFactory)
            {
                this.DeviceUnlocked = false;
            }
            return oError;
        }

        public override SCommunicationError BeginParameterDownload()
        {
            // Without a type, the factory parameters are meant.
            return BeginParameterDownloadFactory();
        }

        public override SCommunicationError BeginParameterDownload(EParameterTypes ParameterType)
        {
            // Adaptive and factory go through the family's virtual methods; any other type is sent
            // as a typed begin.
            if (ParameterType == EParameterTypes.PARAMETER_ADAPTIVE) return BeginParameterDownloadAdaptive();
            if (ParameterType == EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION) return BeginParameterDownloadFactory();
            return BeginParameterDownloadInternal(ParameterType);
        }

        public override SCommunicationError ParameterCommit(bool bAvoidS0)
        {
            return ParameterCommitFactory(bAvoidS0, out _);
        }

        public override SCommunicationError ParameterCommit(bool bAvoidS0, out EXCPCommitErrors oCommitError)
        {
            return ParameterCommitFactory(bAvoidS0, out oCommitError);
        }

        public override SCommunicationError ParameterCommit(EParameterTypes ParameterType, bool bAvoidS0)
        {
            return ParameterCommit(ParameterType, bAvoidS0, out _);
        }

        /// <summary>
        /// Factory parameters go through the box family's factory commit; adaptive parameters of a box
        /// without user command protocol (0.0) through its adaptive commit; the rest as typed commit.
        /// </summary>
        public override SCommunicationError ParameterCommit(EParameterTypes ParameterType, bool bAvoidS0, out EXCPCommitErrors oCommitError)
        {
            if (ParameterType == EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION)
            {
                return ParameterCommitFactory(bAvoidS0, out oCommitError);
            }
            // ReadVersion reports 0.0 when the read fails, so a box whose protocol version could
            // not be read also takes the adaptive path; a null version takes the typed commit.
            if (ParameterType == EParameterTypes.PARAMETER_ADAPTIVE && this.ControlboxVersionInfo.UserCMDProtocolVersion != null && this.ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(0, 0)) <= 0)
            {
                return ParameterCommitAdaptive(out oCommitError);
            }
            return ParameterCommitInternal(ParameterType, bAvoidS0, out oCommitError);
        }

        public override SCommunicationError SendS0ResetCommand()
        {
            return XCPUserCommand(CMD_USER_COMMAND_DO_S0);
        }

        public override SCommunicationError RestartDevice()
        {
            return XCPUserCommand(CMD_USER_COMMAND_RESET);
        }

        #endregion

        #region "Version"

        /// <summary>What the application knows of its bootloader: version and whether it flashes by multicast.</summary>
        public SCommunicationError GetExtendedBootloaderInfo(out StructBootloaderInfo oBootloaderInfo)
        {
            // On error, or with fewer than 4 bytes, the struct keeps its initial values.
            oBootloaderInfo = new StructBootloaderInfo(true);
            SCommunicationError oError = ReadID(out byte[] a, ECBIDData.BOOTLOADER_VERSION, 4);
            if (!oError.IsError && a.Length >= 4)
            {
                // The four ID bytes become major, minor, build and revision.
                oBootloaderInfo.SWVersion = new Version(a[0], a[1], a[2], a[3]);
                // Taken from the cached version info, not read from the box.
                oBootloaderInfo.MultiCastSupport = this.ControlboxVersionInfo.MultiCastSupport;
            }
            return oError;
        }

        private Version ReadVersion(ECBIDData eID)
        {
            SCommunicationError oError = ReadID(out byte[] a, eID, 4);
            // 0.0 marks a failed or short read; callers cannot tell this from a real 0.0.
            if (oError.IsError || a.Length < 4) return new Version(0, 0);
            return new Version(a[0], a[1], a[2], a[3]);
        }

        /// <summary>Reads the version items of the box (application, bootloader, configuration, user command protocol, product type).</summary>
        protected SCommunicationError GetVersionInternal(out StructVersionInfo SVersionInfo)
        {
            // Starts from a copy of the cached version info, so items that are not read keep the
            // cached values.
            SVersionInfo = new StructVersionInfo(this.ControlboxVersionInfo);
            SCommunicationError oError = ReadID(out byte[] aApp, ECBIDData.APP_VERSION, 4);
            // Only a failed APP_VERSION read fails the method; the other items fall back to 0.0 or
            // keep their values.
            if (oError.IsError) return oError;
            SVersionInfo.FirmwareVersion = new Version(aApp[0], aApp[1], aApp[2], aApp[3]);
            SVersionInfo.DiagVersion = ReadVersion(ECBIDData.DIAG_VERSION);
            StructVersionInfo oInfo = SVersionInfo;
            // Works on a local copy that SetVersionInfoItem replaces; the result is then stored
            // back into SVersionInfo.
            SetVersionInfoItem(ref oInfo, ReadVersion(ECBIDData.BOOTLOADER_VERSION), ReadVersion(ECBIDData.CONFIG_VERSION), ReadVersion(ECBIDData.GARROVIKPROTOCOL_VERSION));
            SVersionInfo = oInfo;
            // A 16 bit product type, low byte first; a failed read keeps the copied value.
            if (!ReadID(out byte[] aType, ECBIDData.INTERNAL_PRODUCT_TYPE, 2).IsError && aType.Length >= 2)
            {
                SVersionInfo.InternalProductType = (EInternalProductType)(aType[0] | (aType[1] << 8));
            }
            return oError;
        }

        private static void SetVersionInfoItem(ref StructVersionInfo oInfo, Version oBootloader, Version oConfig, Version oUserCmdProtocol)
        {
            // Builds a new struct from oInfo and sets only the three version fields.
            oInfo = new StructVersionInfo(oInfo)
            {
                BootloaderVersion = oBootloader,
                ConfigVersion = oConfig,
                UserCMDProtocolVersion = oUserCmdProtocol,
            };
        }

        #endregion
    }
}
