/*
 * Declares the contract for a bootloader device on top of IDevice. It covers message and progress
 * callbacks, the port, transfer size, timeouts and retry counts, version and info queries, key
 * download and application start. IMulticastBLDevice adds connect and disconnect over a list of
 * devices, a shared container, and a check that reduces per-device responses to one worst
 * response.
 */
using GarroVik.Communication.Wrapper.Interfaces;
using System;

namespace GarroVik.Communication.Base.BL
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.Base.BL.DataTypes;

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public interface IBootloader : IDevice
    {
        /// <summary>
        /// These are settable callbacks, one taking a text message and one an int. Since they are
        /// properties rather than events, assigning with = replaces any handler set before.
        /// </summary>
        Action<string> InfoUpdateDelegate { get; set; }
        Action<int> PercentageUpdate { get; set; }

        IPortWrapper Port { get; }

        int MaxDataSize
        {
            get;
            set;
        }

        int ReadTimeout
        {
            get;
            set;
        }

        int WriteTimeout
        {
            get;
            set;
        }

        int TransferRetriesRawPacket
        {
            get;
            set;
        }

        int TransferRetriesData
        {
            get;
            set;
        }

        StructBootloaderInfo BootloaderVersionInfo
        {
            get;
            set;
        }

        /// <summary>
        /// AddressOffset is read-only here. A new address is given through SetAddress, which
        /// reports success as a bool.
        /// </summary>
        byte AddressOffset { get; }

        byte[] SendAddressPPPMulticast
        {
            get;
            set;
        }

        byte[] ReceiveAddressPPPMulticast
        {
            get;
            set;
        }

        /// <summary>
        /// Both report success as a bool, unlike the SCommunicationError results of the device
        /// commands below.
        /// </summary>
        bool SetTimeout(int intTimeout);
        bool RestoreTimeout();

        /// <summary>
        /// The second overload adds an explicit int timeout argument.
        /// </summary>
        SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo);
        SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo, int iTimeout);

        /// <summary>
        /// The three GetVersion forms hand back a Version, the info struct, or both, each with a
        /// bool result.
        /// </summary>
        bool GetVersion(out Version oBootloaderVersion);
        bool GetVersion(out StructBootloaderInfo oBootloaderInfo);
        bool GetVersion(out Version oBootloaderVersion, out StructBootloaderInfo oBootloaderInfo);

        EBootloaderClasses GetDeviceType();

        SCommunicationError DownloadKeySetEncrytped(byte[] bArray);
        SCommunicationError StartApplication();

        bool SetAddress(byte aAddress);
    }

    /// <summary>
    /// IDevice is listed again but is already inherited through IBootloader, so listing it adds
    /// nothing.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public interface IMulticastBLDevice : IBootloader, IDevice
    {
        bool MulticastSupport { get; }
        bool MulticastActive { get; }
        byte[] MultiCastSendAddress { get; }

        MulticastBLContainer Container { get; set; }

       SCommunicationError MulticastConnect(System.Collections.Generic.List<IMulticastBLDevice> lstBootloader);
       SCommunicationError MulticastDisconnect(System.Collections.Generic.List<IMulticastBLDevice> lstBootloader);

        /// <summary>
        /// Should not necessary, but currently used by D210 or D211 devices:
        /// After each multicast connect operation the unicast address is switched through these devices, and the device ist switched to multicast the next operation
        /// With this command we can switch the single cast communication back again if necessary
        /// </summary>
       SCommunicationError UnicastReconnect();
       bool CheckMultiCastResponse(System.Collections.Generic.Dictionary<IMulticastBLDevice, System.Collections.Generic.List<byte>> dicResponse, out System.Collections.Generic.List<byte> lstWorstRespone);
       IPortWrapper SerialPort { get; }
        /// <summary>
        /// This has the same name as IBootloader.ReadTimeout but is get-only, so it hides that
        /// property. Through an IMulticastBLDevice reference only the getter is reachable; the
        /// setter needs a cast to IBootloader.
        /// </summary>
        int ReadTimeout { get; }
    }
}
