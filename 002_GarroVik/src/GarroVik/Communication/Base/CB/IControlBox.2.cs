using GarroVik.Communication.Base.DataTypes;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace GarroVik.Communication.Base.CB
{

    /// <summary>
    /// Interface for using LogicDrives
    /// </summary>    
    [EditorBrowsable (EditorBrowsableState.Always)]
    public interface IControlBox : IDevice
    {
        #region ControlBox properties
        /// <summary>
        /// Property for getting/setting the VersionInformations of a LogicDrive
        /// </summary>
        DataTypes.StructVersionInfo ControlboxVersionInfo {
            get;
            set;
        }

        /// <summary>
        /// Minimum and maximum wait in which a reconnect after firmware flashing is expected to
        /// succeed.
        /// </summary>
        int ReconnectAfterFirmwareFlashTimeoutMin {
            get;
        }

        int ReconnectAfterFirmwareFlashTimeoutMax {
            get;
        }

        EDevice DeviceType { get; }

        EDeviceClasses DeviceClassType { get; }
        #endregion

        #region ControlBox Methods

        /// <summary>
        /// Opens the serial interface
        /// </summary>
        new SCommunicationError InitSerialInterface ();

        /// <summary>
        /// Connects to the device
        /// </summary>
        new SCommunicationError Connect();

        /// <summary>
        /// Disconnects from the controlbox
        /// </summary>
        new SCommunicationError Disconnect();

        /// <summary>
        /// While true, unicast calls may not reach only this box.
        /// </summary>
        bool MulticastActive { get; }

        /// <summary>
        /// Sends a command packet and receives an answer packet
        /// </summary>
        SCommunicationError Command(byte[] aPacketToSend, int iBytesToSend, out byte[] aPacketToReceive, int iBytesToReceive);

        #region Read Member

        /// <summary>
        /// Gets an amount of data from the device starting at the iAddress.
        /// </summary>
        /// <param name="EDataLocation">Memory Type</param>
        /// <param name="aReadData">Holds the read data</param>
        /// <param name="lAddress">Start address</param>
        /// <param name="iBytesToRead">Amount of bytes to read</param>
        SCommunicationError Read (CB.DataTypes.EDataLocation EDataLocation, out byte [] aReadData, long lAddress, int iBytesToRead);
        /// <summary>
        /// iReadChunkSize splits the read into several requests of at most that many bytes.
        /// </summary>
        SCommunicationError Read(CB.DataTypes.EDataLocation EDataLocation, out byte[] aReadData, long lAddress, int iBytesToRead, int iReadChunkSize);

        /// <summary>
        /// The Enum selects an ID field in place of a numeric address.
        /// </summary>
        SCommunicationError ReadID(out byte [] aReadData, Enum lAddress, int iBytesToRead);
        SCommunicationError ReadID(out byte[] aReadData, Enum lAddress, int iBytesToRead, int iReadChunkSize);

        /// <summary>
        /// Gets an amount of data from the device starting at the iAddress.
        /// </summary>        
        /// <param name="aReadData">Holds the read data</param>
        /// <param name="lAddress">Start address</param>
        /// <param name="iBytesToRead">Amount of bytes to read</param>
        SCommunicationError Read(out byte[] aReadData, Int64 lAddress, int iBytesToRead);

        /// <summary>
        /// Also returns the version that the address layout belongs to.
        /// </summary>
        SCommunicationError Read (out System.Version oVersion, out byte[] aReadData, long lAddress, int iBytesToRead);
        /// <summary>
        /// Gets an amount of parameters from the device.
        /// </summary>        
        /// <param name="aReadData">Holds the read data</param>
        /// <param name="iParameterID">Parameter ID</param>
        /// <param name="iBytesToRead">Amount of bytes to read</param>
        SCommunicationError Read (DataTypes.EParameterTypes EParameterType, int iParameterID, out byte [] aReadData, int iBytesToRead, bool bFirstRead);

        #endregion Read Member

        #region Write Member

        /// <summary>
        /// Sends an amount of data starting at iAddress to the device. 
        /// If data equals 0 the last shadow data will be written.
        /// </summary>
        /// <param name="EDataLocation">Memory Type</param>
        /// <param name="aWriteData">Holds the wrote data</param>
        /// <param name="lAddress">Start address</param>
        /// <param name="iBytesToWrite">Amount of bytes to write</param>
        SCommunicationError Write (CB.DataTypes.EDataLocation EDataLocation, byte [] aWriteData, long lAddress, int iBytesToWrite);

        /// <summary>
        /// Writes without a data location, so the implementation's default memory applies.
        /// </summary>
        SCommunicationError Write (byte [] aWriteData, long lAddress, int iBytesToWrite);

        SCommunicationError Write (System.Version oVersion, byte [] aWriteData, long lAddress, int iBytesToWrite);

        /// <summary>
        /// bFirstWrite marks the first write of a sequence, matching bFirstRead.
        /// </summary>
        SCommunicationError Write (DataTypes.EParameterTypes EParameterType, int iParameterID, byte [] aWriteData, bool bFirstWrite);
        #endregion Write Member       

        #region other stuff

        bool IsDongleConnected ();

        /// <summary>
        /// Maps a device enum to its product description; GetDeviceType does the reverse from
        /// product type, variant and channel count.
        /// </summary>
        SProduct GetProductInfo (EDevice oDevice);        
        EInternalProductType GetProductType (EDevice oDevice);
        EDevice GetDeviceType (EInternalProductType oProdType, EInternalProductVariant oProdVariant, int iMFChannels);
        string GetDeviceDisplayName (EInternalProductType oProdType, EInternalProductVariant oProductVariant, int iMFChannels);
        /// <summary>
        /// Display name variant used when the device is reached through a dongle.
        /// </summary>
        string GetDongleDeviceDisplayName (EInternalProductType oProdType, EInternalProductVariant oProductVariant, int iMFChannels);
        #endregion

        /// <summary>
        /// Checks if the CB is connected and ready to receive commands.
        /// </summary>
        bool IsOnline ();

        /// <summary>
        /// Sends the Burst to wakeup the CB
        /// </summary>
        bool SendBurst ();

        /// <summary>
        /// Gets the Version Informations (FW, HW, IU, DP)
        /// </summary>
        /// <param name="SVersionInfo">Data container to return the version informations</param>
        /// <returns>A <see cref="SCommunicationError"/> that holds the resulting error level</returns>
        SCommunicationError GetVersion(out DataTypes.StructVersionInfo SVersionInfo);

        /// <summary>
        /// Asks the drive to make itself identifiable, e.g. for locating it among several.
        /// </summary>
        SCommunicationError IdentifyDrive();

        /// <summary>
        /// The device reports which checksum type it used over lBlockSize bytes from lAddress.
        /// </summary>
        SCommunicationError GetChecksum(out DataTypes.EChecksumType EChecksumType, out long lCalculatedChecksum, long lAddress, long lBlockSize);

        /// <summary>
        /// This command sets all necessary settings in order to download the parameters to the RAM.
        /// Furthermore it sets LD to 48V, all inputs and outputs into default state and stops the external supply voltage monitoring.
        /// After this command the parameters can written to the RAM.
        /// </summary>
        SCommunicationError BeginParameterDownload ();
        /// <summary>
        /// Restricts the download preparation to one parameter type; the overload without it covers
        /// the default set.
        /// </summary>
        SCommunicationError BeginParameterDownload (DataTypes.EParameterTypes ParameterType);

        /// <summary>
        /// Finishes the whole parameter download with commit.
        /// </summary>
        SCommunicationError ParameterCommit(bool bAvoidS0);
        /// <summary>
        /// bAvoidS0 controls whether the commit may trigger the S0 reset; the out overloads report
        /// why a commit failed.
        /// </summary>
        SCommunicationError ParameterCommit (DataTypes.EParameterTypes ParameterType, bool bAvoidS0);

        SCommunicationError ParameterCommit (bool bAvoidS0, out ControlBoxXCP.EXCPCommitErrors oCommitError);
        SCommunicationError ParameterCommit (DataTypes.EParameterTypes ParameterType, bool bAvoidS0, out ControlBoxXCP.EXCPCommitErrors oCommitError);

        /// <summary>
        /// Single parameter commit pairs with SingleBeginParameterDownload for the same
        /// EParameterTypes value.
        /// </summary>
        SCommunicationError SingleParameterCommit (DataTypes.EParameterTypes EParameterType, out ControlBoxXCP.EXCPCommitErrors oCommitError);
        SCommunicationError SingleParameterCommit (DataTypes.EParameterTypes EParameterType);
        SCommunicationError SingleBeginParameterDownload (DataTypes.EParameterTypes EParameterType);

        SCommunicationError UserCommand (byte[] aUserCommand, out byte[] aReceivedData, int iDataBytesToReceive);
        SCommunicationError UserCommand (byte[] aCommand);

        /// <summary>
        /// Blocks until the count of received bytes is reached or the timeout passes and returns
        /// the bytes received.
        /// </summary>
        long WaitForBytesReceived (int iBytesToReceive);
        long WaitForBytesReceived (int iBytesToReceive, int iTimeout);

        SCommunicationError WriteInternalProductInfo (byte[] aInternalProductInfo);
        SCommunicationError WriteIUCharacteristic (byte[] aIUCharacteristic);
        SCommunicationError WriteHWCalibrationData(byte[] aHWCalibrationData);
        /// <summary>
        /// S0 reset and reload default change device state and should not run in the middle of a
        /// parameter download.
        /// </summary>
        SCommunicationError SendS0ResetCommand();
        SCommunicationError SendS0ReloadDefault();
        SCommunicationError RestartDevice();
        SCommunicationError ClearFaultMemory ();
        SCommunicationError ClearCurrents ();
        SCommunicationError ClearDriveStatistics();
        SCommunicationError SetParametrizationTestMode ();

        string GetDeviceTypeName();

        /// <summary>
        /// Three ways into the bootloader: application bootloader, ROM bootloader, and a plain
        /// jump.
        /// </summary>
        SCommunicationError EnterBootloader ();
        SCommunicationError EnterROMBootloader ();
        SCommunicationError GotoBootloader ();
        /// <summary>
        /// Returns a count or time from the reconnect, bounded by the
        /// ReconnectAfterFirmwareFlashTimeout values.
        /// </summary>
        long ReconnectAfterFlashing ();

        EDevice GetDeviceTypeEnum ();
        EDeviceClasses GetDeviceClassEnum ();


        SCommunicationError ReadProductionData (out string sData);
        SCommunicationError ReadProductionDataRaw (out byte [] aData);
        SCommunicationError WriteProductionData (string sProductionDataString);
        SCommunicationError WriteProductionDataRaw (byte [] aData);

        /// <summary>
        /// The diagnosis version decides how fault entries are decoded, so read it before
        /// ReadFaultEntries.
        /// </summary>
        SCommunicationError ReadFaultEntryDiagVersion(out Version DiagVersion);
        SCommunicationError ReadNumberOfLoggedFaults(out int iLoggedFaults);
        SCommunicationError ReadFaultEntries(out List<Base.DataTypes.Fault.StructFaultEntry> SFaultEntries);
        #endregion
    }
}
