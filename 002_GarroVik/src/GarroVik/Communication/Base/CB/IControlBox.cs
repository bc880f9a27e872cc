/*
 * Declares the command set of a control box device on top of IDevice. It covers connection setup,
 * raw commands, and reads and writes by data location, address, version or parameter ID. It also
 * covers parameter download and commit, dongle and product lookups, resets and clears, bootloader
 * entry, production data and the fault log. Most commands return an SCommunicationError and hand
 * data back through out parameters. IMultiDeviceControlBox extends neither IControlBox nor IDevice
 * and adds only a search for slaves.
 */
using System;
using System.Collections.Generic;
using System.IO.Ports;
using ControlBoxXCP;

namespace GarroVik.Communication.Base.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using global::GarroVik.Communication;
    using Wrapper.Interfaces;
    using GarroVik.Communication.Base.DataTypes.Fault;

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public interface IControlBox  : IDevice
    {
        CB.DataTypes.StructVersionInfo ControlboxVersionInfo{get ; set ; }
        int ReconnectAfterFirmwareFlashTimeoutMin {get ; }
        int ReconnectAfterFirmwareFlashTimeoutMax{ get; }
        EDevice DeviceType { get; }
        EDeviceClasses DeviceClassType { get; }

        /// <summary>
        /// InitSerialInterface, Connect and Disconnect repeat IDevice members with the same
        /// signatures and so hide the inherited ones. One public method in an implementing class
        /// satisfies both.
        /// </summary>
        SCommunicationError InitSerialInterface();

        SCommunicationError Connect();
        SCommunicationError Disconnect();
        bool MulticastActive { get; }

        /// <summary>
        /// Byte counts are passed separately from the arrays: iBytesToSend for the outgoing packet,
        /// and iBytesToReceive for the reply returned in aPacketToReceive.
        /// </summary>
        SCommunicationError Command (Byte[] aPacketToSend, int iBytesToSend, out Byte[] aPacketToReceive, int iBytesToReceive);
        /// <summary>
        /// Both overloads address by a data location and a long address. The second adds
        /// iReadChunkSize.
        /// </summary>
        SCommunicationError Read(CB.DataTypes.EDataLocation EDataLocation, out Byte[] aReadData, long lAddress, int iBytesToRead);
        SCommunicationError Read(CB.DataTypes.EDataLocation EDataLocation, out Byte[] aReadData, long lAddress, int iBytesToRead, int iReadChunkSize);
        /// <summary>
        /// The address is typed System.Enum, so any enum value is accepted at compile time. The
        /// type does not check which ID it names.
        /// </summary>
        SCommunicationError ReadID(out Byte[] aReadData, Enum lAddress, int iBytesToRead);
        SCommunicationError ReadID(out Byte[] aReadData, Enum lAddress, int iBytesToRead, int iReadChunkSize);

        SCommunicationError Read(out Byte[] aReadData, long lAddress, int iBytesToRead);
        SCommunicationError Read(out Version oVersion, out Byte[] aReadData, long lAddress, int iBytesToRead);
        /// <summary>
        /// This read picks the item by parameter type and ID rather than by address, with a
        /// bFirstRead flag.
        /// </summary>
        SCommunicationError Read(CB.DataTypes.EParameterTypes EParameterType, int iParameterID, out Byte[] aReadData, int iBytesToRead , bool bFirstRead);
        SCommunicationError Write(CB.DataTypes.EDataLocation EDataLocation, Byte[] aWriteData, long lAddress, int iBytesToWrite);
        SCommunicationError Write(Byte[] aWriteData, long lAddress, int iBytesToWrite);
        SCommunicationError Write(Version oVersion, Byte[] aWriteData, long lAddress, int iBytesToWrite);
        /// <summary>
        /// Unlike the address-based writes, this one takes no byte count alongside aWriteData.
        /// </summary>
        SCommunicationError Write(CB.DataTypes.EParameterTypes EParameterType, int iParameterID, Byte[] aWriteData, bool bFirstWrite);

        bool IsDongleConnected();
        /// <summary>
        /// These lookups map between EDevice and the pair of product type and variant plus a
        /// channel count, in both directions, and also to display names.
        /// </summary>
        SProduct GetProductInfo(EDevice oDevice);
        EInternalProductType GetProductType(EDevice oDevice);
        EDevice GetDeviceType(EInternalProductType oProdType, EInternalProductVariant oProdVariant, int iMFChannels);
        string GetDeviceDisplayName(EInternalProductType oProdType, EInternalProductVariant oProductVariant, int iMFChannels);
        string GetDongleDeviceDisplayName(EInternalProductType oProdType, EInternalProductVariant oProductVariant, int iMFChannels);

        bool IsOnline();

        bool SendBurst();


        /// <summary>
        /// Retrieves the version information
        /// </summary>
        SCommunicationError GetVersion(out CB.DataTypes.StructVersionInfo SVersionInfo);

        /// <summary>
        /// Identifies the drive
        /// </summary>
        SCommunicationError IdentifyDrive();

        /// <summary>
        /// Gets the data checksum
        /// </summary>
        SCommunicationError GetChecksum(out CB.DataTypes.EChecksumType EChecksumType, out long lCalculatedChecksum, long lAddress, long lBlockSize);

        /// <summary>
        /// Writes Parameter
        /// </summary>
        SCommunicationError BeginParameterDownload();
        /// <summary>
        /// Each BeginParameterDownload form has a ParameterCommit form with the same optional
        /// EParameterTypes argument.
        /// </summary>
        SCommunicationError BeginParameterDownload(CB.DataTypes.EParameterTypes ParameterType);
        
        SCommunicationError ParameterCommit(bool bAvoidS0);
        SCommunicationError ParameterCommit(CB.DataTypes.EParameterTypes ParameterType, bool bAvoidS0);

        /// <summary>
        /// These two forms also return the commit error through oCommitError, alongside the
        /// SCommunicationError result.
        /// </summary>
        SCommunicationError ParameterCommit(bool bAvoidS0, out EXCPCommitErrors oCommitError);
        SCommunicationError ParameterCommit(CB.DataTypes.EParameterTypes ParameterType, bool bAvoidS0, out EXCPCommitErrors oCommitError);

        /// <summary>
        /// Single Parameter commit for LogicDrives
        /// </summary>
        SCommunicationError SingleParameterCommit(CB.DataTypes.EParameterTypes EParameterType, out EXCPCommitErrors oCommitError);
        SCommunicationError SingleParameterCommit(CB.DataTypes.EParameterTypes EParameterType);


        /// <summary>
        /// Single parameter download of types LOGICDRIVE_LOCAL and LOGICDRIVE_GLOBAL for 5.9 ControlBoxes
        /// </summary>
        SCommunicationError SingleBeginParameterDownload(CB.DataTypes.EParameterTypes EParameterType);

        /// <summary>
        /// Sends user commands
        /// </summary>
        SCommunicationError UserCommand(Byte[] aUserCommand, out Byte[] aReceivedData, int iDataBytesToReceive);
        /// <summary>
        /// Send-only form, with no out buffer and no count of bytes to receive.
        /// </summary>
        SCommunicationError UserCommand(Byte[] aCommand);
        
        /// <summary>
        /// Returns a long rather than an SCommunicationError. The second form adds a timeout.
        /// </summary>
        long WaitForBytesReceived(int iBytesToReceive);

        long WaitForBytesReceived(int iBytesToReceive, int iTimeout);


        /// <summary>
        /// Writes the InternalProduct Information
        /// </summary>
        SCommunicationError WriteInternalProductInfo(Byte[] aInternalProductInfo);

        /// <summary>
        /// Writes the IU characteristic
        /// </summary>
        SCommunicationError WriteIUCharacteristic(Byte[] aIUCharacteristic);

        /// <summary>
        /// Writes the hardware calibration data
        /// </summary>
        SCommunicationError WriteHWCalibrationData(Byte[] aHWCalibrationData);

        /// <summary>
        /// Sends a S0 command
        /// </summary>
        SCommunicationError SendS0ResetCommand();

        SCommunicationError SendS0ReloadDefault();

        SCommunicationError RestartDevice();

        /// <summary>
        /// Commands the drive to clear all faults and statistics data in the drives RAM
        /// </summary>
        SCommunicationError ClearFaultMemory();
       
        /// <summary>
        /// Clears the current measurement
        /// </summary>
        SCommunicationError ClearCurrents();

        /// <summary>
        /// Clears the Drive Statistic estimations
        /// </summary>
        SCommunicationError ClearDriveStatistics();
        
        SCommunicationError SetParametrizationTestMode();

        string GetDeviceTypeName();
        SCommunicationError EnterBootloader();
        SCommunicationError EnterROMBootloader();
        SCommunicationError GotoBootloader();
        /// <summary>
        /// ReconnectAfterFlashing returns a long, while the bootloader entry commands above return
        /// SCommunicationError.
        /// </summary>
        long ReconnectAfterFlashing();

        /// <summary>
        /// These have the same return types as the DeviceType and DeviceClassType properties.
        /// </summary>
        EDevice GetDeviceTypeEnum();
        EDeviceClasses GetDeviceClassEnum();

        /// <summary>
        /// Production data is read as a string or as raw bytes, with a matching write for each
        /// form.
        /// </summary>
        SCommunicationError ReadProductionData(out string sData);
        SCommunicationError ReadProductionDataRaw(out Byte[] aData);

        SCommunicationError WriteProductionData(string sProductionDataString);
        SCommunicationError WriteProductionDataRaw(byte[] aData);
        
        /// <summary>
        /// Fault log access is split into three reads: the diagnostic version, the number of logged
        /// faults, and the entries as StructFaultEntry items.
        /// </summary>
        SCommunicationError ReadFaultEntryDiagVersion(out Version DiagVersion);
        SCommunicationError ReadNumberOfLoggedFaults(out int iLoggedFaults);
        SCommunicationError ReadFaultEntries(out List<StructFaultEntry> SFaultEntries);

    }

    /// <summary>
    /// Extra Interface for multi device capable devices, aka Controlbox 5.9, 
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public interface IMultiDeviceControlBox
    {
        /// <summary>
        /// oResult is a Flags value, so several errors can be set at once. For example,
        /// DUPLICATE_TX_ADDRESS_ERROR and DUPLICATE_RX_ADDRESS_ERROR combine to 0x06, and NONE (0)
        /// means no bit is set.
        /// </summary>
        SCommunicationError Search4Slaves(out List<byte[]> lbSlaveList, out CB.DataTypes.EMultiDeviceErrors oResult);
    }
}
